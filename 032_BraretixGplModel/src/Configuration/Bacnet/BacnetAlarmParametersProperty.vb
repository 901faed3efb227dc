' Groups the alarm settings of a BACnet object into one structure property: a time delay in
' seconds, a notification class instance, high and low limits with a dead band, event and limit
' enable bit fields, and a notify type. The constructor registers each element under a string key,
' and the typed read-only properties fetch them back by the same key, so a key renamed in one
' place must be renamed in the other. Construction names the bit entries, locks the time delay
' unit, applies the defaults and then saves.
#Region "Imports"

Imports Braretix.Network.Data.Bacnet.Asn
Imports Braretix.Gpl.Model.Configuration.Common

#End Region

Namespace Configuration.Bacnet
Public Class BacnetAlarmParametersProperty
    Inherits StructureProperty

#Region "Public Properties"

    Public ReadOnly Property TimeDelay As ScalarWithUnitsProperty
        Get
            Return GetElement(Of ScalarWithUnitsProperty)("TimeDelay")
        End Get
    End Property

    Public ReadOnly Property NotificationClassInstance As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("NotificationClassInstance")
        End Get
    End Property

    Public ReadOnly Property HighLimit As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("HighLimit")
        End Get
    End Property

    Public ReadOnly Property LowLimit As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("LowLimit")
        End Get
    End Property

    Public ReadOnly Property DeadBand As ScalarProperty
        Get
            Return GetElement(Of ScalarProperty)("DeadBand")
        End Get
    End Property

    Public ReadOnly Property EventEnable As ExtendedBitFieldProperty
        Get
            Return GetElement(Of ExtendedBitFieldProperty)("EventEnable")
        End Get
    End Property

    Public ReadOnly Property LimitEnable As ExtendedBitFieldProperty
        Get
            Return GetElement(Of ExtendedBitFieldProperty)("LimitEnable")
        End Get
    End Property

    Public ReadOnly Property NotifyType As EnumerationProperty(Of BacnetAlarmNotifyType)
        Get
            Return GetElement(Of EnumerationProperty(Of BacnetAlarmNotifyType))("NotifyType")
        End Get
    End Property
#End Region

#Region "Constructor"
    Sub New(owner As Object, name As String)
        MyBase.New(owner, name)

        AddNewElement(New ScalarWithUnitsProperty(Me, "TimeDelay", ScalarPropertyType.UnsignedInteger16Bits, Network.Data.Units.EngineeringUnits.Seconds))
        AddNewElement(New ScalarProperty(Me, "NotificationClassInstance", ScalarPropertyType.UnsignedInteger8Bits))
        AddNewElement(New ScalarProperty(Me, "HighLimit", ScalarPropertyType.Real32Bits))
        AddNewElement(New ScalarProperty(Me, "LowLimit", ScalarPropertyType.Real32Bits))
        AddNewElement(New ScalarProperty(Me, "DeadBand", ScalarPropertyType.Real32Bits))
        ' The arrays passed here decide how many bit entries each field has: four for EventEnable
        ' and three for LimitEnable, matching the indexes renamed below.
        AddNewElement(New ExtendedBitFieldProperty(Me, "EventEnable", {5, 1, 1, 1}))
        AddNewElement(New ExtendedBitFieldProperty(Me, "LimitEnable", {6, 1, 1}))
        AddNewElement(New EnumerationProperty(Of BacnetAlarmNotifyType)(Me, "NotifyType", AsnPrimitiveType.UnsignedInteger8Bits))

        EventEnable.Bits(0).ChangeName("Reserved")
        EventEnable.Bits(1).ChangeName("ToNormal")
        EventEnable.Bits(2).ChangeName("ToFault")
        EventEnable.Bits(3).ChangeName("ToOffNormal")

        LimitEnable.Bits(0).ChangeName("Reserved")
        LimitEnable.Bits(1).ChangeName("HighLimit")
        LimitEnable.Bits(2).ChangeName("LowLimit")

        ' Locks TimeDelay to the seconds unit it was created with.
        TimeDelay.FreezeUnits = True

        ' Defaults are applied before Save, so the saved state already holds them rather than the
        ' bare constructor values.
        ResetToDefaultValues()

        Save()
    End Sub
#End Region

    ''' <summary>
    ''' Can be called again after construction. It leaves the Reserved entry at index 0 of both bit
    ''' fields untouched and sets only the named entries. The defaults enable all three event
    ''' transitions and disable both limit checks, so the zero high and low limits have no effect
    ''' until a limit is enabled.
    ''' </summary>
    Public Sub ResetToDefaultValues()
        DeadBand.Value = 0
        TimeDelay.Value = 0
        NotifyType.Value = BacnetAlarmNotifyType.Alarm
        NotificationClassInstance.Value = 1
        EventEnable.Bits(1).Value = 1 'ToNormal
        EventEnable.Bits(2).Value = 1 'ToFault
        EventEnable.Bits(3).Value = 1 'TOOffNormal
        HighLimit.Value = 0
        LowLimit.Value = 0
        LimitEnable.Bits(1).Value = 0 'HighLimit
        LimitEnable.Bits(2).Value = 0 'LowLimit
    End Sub


End Class
End Namespace
