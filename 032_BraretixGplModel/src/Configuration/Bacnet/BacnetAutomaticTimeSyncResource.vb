' Defines two BACnet time synchronization resources that follow one pattern: each accessor looks
' up an entry by name in the base Properties collection and casts it, and InitializeProperties
' creates those entries under the same names. A key renamed on only one side therefore breaks the
' lookup or the cast. The automatic resource keeps separate local and UTC recipient lists, each
' with parallel name and type arrays, plus an interval, an alignment flag and an offset. The
' manual resource holds one recipient and a flag that chooses UTC or local time. Each
' InitializeProperties adds its properties, applies defaults only when new, and ends by calling
' Save.
Imports Braretix.Shared.Application
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Attributes
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports System.Runtime.Serialization

Namespace Configuration.Bacnet
''' <summary>
''' Resource for periodic time sync. The flags are combined with Or, so one index, one resource,
''' sharing and the inactive state are all allowed together.
''' </summary>
<Serializable(),
   System.ComponentModel.Description("Automatic Time Sync"),
   DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
   ResourceConfigurationInfo("AutomaticTimeSync")>
Public Class BacnetAutomaticTimeSyncResource
    Inherits BacnetResource

    Public ReadOnly Property Recipients As DynamicArrayProperty(Of BacnetRecipientProperty)
        Get
            ' The direct cast throws InvalidCastException if the stored entry is not this exact
            ' generic type. Every other accessor in both classes works the same way.
            Return CType(Me.Properties("Recipients"), DynamicArrayProperty(Of BacnetRecipientProperty))
        End Get
    End Property

    Public ReadOnly Property UtcRecipients As DynamicArrayProperty(Of BacnetRecipientProperty)
        Get
            Return CType(Me.Properties("UtcRecipients"), DynamicArrayProperty(Of BacnetRecipientProperty))
        End Get
    End Property

    Public ReadOnly Property TimeSyncInterval As ScalarWithUnitsProperty
        Get
            Return CType(Me.Properties("TimeSyncInterval"), ScalarWithUnitsProperty)
        End Get
    End Property

    Public ReadOnly Property AlignInterval As BooleanProperty
        Get
            Return CType(Me.Properties("AlignInterval"), BooleanProperty)
        End Get
    End Property

    Public ReadOnly Property IntervalOffset As ScalarWithUnitsProperty
        Get
            Return CType(Me.Properties("IntervalOffset"), ScalarWithUnitsProperty)
        End Get
    End Property

    Public ReadOnly Property RecipientNames As DynamicArrayProperty(Of StringProperty)
        Get
            Return CType(Me.Properties("RecipientNames"), DynamicArrayProperty(Of StringProperty))
        End Get
    End Property

    Public ReadOnly Property UtcRecipientNames As DynamicArrayProperty(Of StringProperty)
        Get
            Return CType(Me.Properties("UtcRecipientNames"), DynamicArrayProperty(Of StringProperty))
        End Get
    End Property

    Public ReadOnly Property RecipientTypes As ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType))
        Get
            Return CType(Me.Properties("RecipientTypes"), ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType)))
        End Get
    End Property

    Public ReadOnly Property UtcRecipientTypes As ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType))
        Get
            Return CType(Me.Properties("UtcRecipientTypes"), ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType)))
        End Get
    End Property

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    ''' <summary>
    ''' Deserialization constructor for this Serializable type. It only forwards to the base
    ''' constructor.
    ''' </summary>
    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
        ' Each recipient list holds zero to five entries. The names and types arrays below keep
        ' the same five-slot limit.
        MyBase.Properties.Add(New DynamicArrayProperty(Of BacnetRecipientProperty)(Me, "Recipients", 0, 5))
        MyBase.Properties.Add(New DynamicArrayProperty(Of BacnetRecipientProperty)(Me, "UtcRecipients", 0, 5))
        ' Both time values are stored in milliseconds and shown in minutes, with the shown unit
        ' frozen further down.
        MyBase.Properties.Add(New ScalarWithUnitsProperty(Me, "TimeSyncInterval", ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.Milliseconds))
        MyBase.Properties.Add(New BooleanProperty(Me, "AlignInterval"))
        MyBase.Properties.Add(New ScalarWithUnitsProperty(Me, "IntervalOffset", ScalarPropertyType.UnsignedInteger32Bits, EngineeringUnits.Milliseconds))
        MyBase.Properties.Add(New DynamicArrayProperty(Of StringProperty)(Me, "RecipientNames", 0, 5, New Object() {32}))
        MyBase.Properties.Add(New DynamicArrayProperty(Of StringProperty)(Me, "UtcRecipientNames", 0, 5, New Object() {32}))
        ' The recipient and name lists are dynamic, from zero to five entries. The type arrays are
        ' fixed-size arrays of five, so they carry five entries whatever number of recipients is
        ' set.
        MyBase.Properties.Add(New ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType))(Me, "RecipientTypes", 5, New Object() {1}))
        MyBase.Properties.Add(New ArrayProperty(Of EnumerationProperty(Of BacnetRecipientType))(Me, "UtcRecipientTypes", 5, New Object() {1}))

        ' The units are assigned before FreezeUnits is set, so the frozen unit is minutes. For
        ' example, a 15-minute interval is 15 times 60000 = 900000 ms in storage.
        Me.TimeSyncInterval.Units = UnitsManager.GetUnit(EngineeringUnits.Minutes)
        Me.IntervalOffset.Units = UnitsManager.GetUnit(EngineeringUnits.Minutes)
        Me.TimeSyncInterval.FreezeUnits = True
        Me.IntervalOffset.FreezeUnits = True

        ' Names and types are kept in the configuration but left out of the binary stream. Only
        ' the recipients themselves are written there.
        Me.RecipientNames.IncludeInBinaryStream = False
        Me.UtcRecipientNames.IncludeInBinaryStream = False
        Me.RecipientTypes.IncludeInBinaryStream = False
        Me.UtcRecipientTypes.IncludeInBinaryStream = False

        ' Defaults are applied only to a new resource, so values from a deserialized resource are
        ' kept. The interval default is 15 minutes.
        If Me.IsNew Then
            Me.TimeSyncInterval.Value = 15
            Me.AlignInterval.Value = True
            Me.IntervalOffset.Value = 0
        End If

        ' Unused recipient slots in the binary stream are padded with 255 bytes.
        Me.Recipients.PaddingByteValue = 255
        Me.UtcRecipients.PaddingByteValue = 255

        ' Save runs last, after every property, unit, stream flag and default above has been set.
        Me.Save()
    End Sub
End Class

''' <summary>
''' Resource for a time sync sent to a single recipient, with no interval, alignment or offset
''' settings.
''' </summary>
<Serializable(),
 System.ComponentModel.Description("Manual Time Sync"),
 DefaultResourceMode(ResourceMode.SingleIndex Or ResourceMode.SingleResource Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed),
 ResourceConfigurationInfo("ManualTimeSync")>
Public Class BacnetManualTimeSyncResource
    Inherits BacnetResource


    Public ReadOnly Property UtcTimeSync As BooleanProperty
        Get
            Return CType(Me.Properties("UtcTimeSync"), BooleanProperty)
        End Get
    End Property

    Public ReadOnly Property Recipient As BacnetRecipientProperty
        Get
            Return CType(Me.Properties("Recipient"), BacnetRecipientProperty)
        End Get
    End Property

    Public Sub New(index As Integer)
        MyBase.New(index)
    End Sub

    Protected Sub New(info As SerializationInfo, context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Protected Overrides Sub InitializeProperties()
        MyBase.Properties.Add(New BooleanProperty(Me, "UtcTimeSync"))
        ' Unlike the automatic resource, there is a single recipient property here rather than a
        ' list, and it has no name or type companions.
        MyBase.Properties.Add(New BacnetRecipientProperty(Me, "Recipient"))

        ' Local time is the default for a new resource. A loaded resource keeps its saved choice.
        If Me.IsNew Then Me.UtcTimeSync.Value = False

        ' Save is called after the default is applied, in the same order as in the automatic
        ' resource.
        Me.Save()
    End Sub
End Class
End Namespace
