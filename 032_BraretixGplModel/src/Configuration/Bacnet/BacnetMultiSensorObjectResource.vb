' Defines two BACnet input object resources for a multi-sensor, one for illuminance and one for
' remote temperature, which share the same properties: name, unit, change-of-value (COV) timing
' and increment, type and visibility. Each class registers its properties in InitializeProperties
' and reads them back through typed accessors by name. Each class builds its object identifier
' from a fixed base instance number plus a fixed step per index. Whenever ObjectUnit changes, and
' again after deserialization, the base unit of the COV increment is realigned with ObjectUnit and
' a value change is announced. When a relation targets the object, the display name is borrowed
' from the multi-sensor at the source of that relation.
Imports System.Runtime.Serialization
Imports Braretix.Gpl.Model.Configuration
Imports Braretix.Gpl.Model.Configuration.Common
Imports Braretix.Network.Data.Bacnet
Imports Braretix.Network.Data.Units
Imports Braretix.Shared.Properties

Namespace Configuration.Bacnet

    ''' <summary>
    ''' Illuminance input of a multi-sensor; its COV increment starts in lux and then follows
    ''' ObjectUnit through UpdateCovIncrementUnit.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Multi Sensor Illuminance Object")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <FixedResourceQuantity(Integer.MaxValue)> _
    Public Class BacnetMultiSensorIlluminanceObjectResource

        Inherits BacnetObjectResource

        ''' <summary>
        ''' Base instance number for this class; each index adds IndexOffsetMultiplier, so index 0
        ''' maps to 7002, index 1 to 7102 and index 3 to 7302.
        ''' </summary>
        Private Const ObjectInstanceIdOffset = 7002
        Private Const IndexOffsetMultiplier = 100


        ''' <summary>
        ''' Each accessor looks a property up by the exact name registered in InitializeProperties,
        ''' so the two strings must be changed together.
        ''' </summary>
        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return Properties.Item("ObjectName")
            End Get
        End Property
        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return Properties.Item("ObjectUnit")
            End Get
        End Property
        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovPeriod")
            End Get
        End Property
        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovMinSendTime")
            End Get
        End Property
        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovIncrement")
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Properties.Item("ObjectType")
            End Get
        End Property
        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return Properties.Item("Visible")
            End Get
        End Property
        ''' <summary>
        ''' Always Analog here, so GetObjectIdentifier reaches its Case Else branch and reports an
        ''' AnalogInput object.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        ''' <summary>
        ''' The index given here is the Index used in the identifier arithmetic.
        ''' </summary>
        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        ''' <summary>
        ''' Deserialization constructor; OnAfterDeserialization later recomputes the COV increment
        ''' unit from the restored ObjectUnit.
        ''' </summary>
        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Registers the seven properties that the accessors above look up, then assigns their
        ''' defaults.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits, UnitsManager.GetUnit(EngineeringUnits.Lux)))
            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "Visible"))

            ' Defaulting ObjectUnit to lux matches the lux unit that CovIncrement was created
            ' with, so the unit and the increment agree from the start.
            ObjectUnit.Value = EngineeringUnits.Lux
            ' Visible is left out of the binary stream; the other properties are included.
            Visible.IncludeInBinaryStream = False
            ' COV defaults: minimum send time of 5 s, period of 300 s, and an increment of 1 in
            ' the current unit.
            CovMinSendTime.Value = 5
            CovPeriod.Value = 300
            CovIncrement.Value = 1
            CovIncrement.FreezeUnits = True

            ' Save runs last so that the saved state already holds the defaults above.
            Save()
        End Sub

        Public Overrides Function GetDefaultNameToDisplay() As String
            ' The source of the first targeting relation must be a BacnetMultiSensorResource,
            ' because CType throws InvalidCastException for any other type; with no relations, the
            ' base name is used.
            If (GetRelationsAsTarget().Count > 0) Then
                Return CType(Me.GetRelationsAsTarget()(0).FromResource, BacnetMultiSensorResource).GetDefaultNameToDisplay()
            Else
                Return MyBase.GetDefaultNameToDisplay()
            End If
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            Select Case Me.GetObjectType()
                ' Instance number is the offset plus Index times 100, so index 2 gives 7202; the
                ' object type only selects the input kind.
                Case BacnetObjectType.Binary : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
                Case BacnetObjectType.MultiState : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
                Case Else : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
            End Select

        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' The base handler runs first; only a change to ObjectUnit re-derives the unit of the
            ' increment.
            If (e.Property Is ObjectUnit) Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            ' Runs after the base has restored every property, so ObjectUnit already holds its
            ' deserialized value.
            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' NoUnits clears the base units to Nothing; any other ObjectUnit value is cast to
        ''' EngineeringUnits and resolved through UnitsManager, so Lux resolves to the lux unit.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If (ObjectUnit.Value = EngineeringUnits.NoUnits) Then
                ' We need to flag the unit as dynamic to be able later to change it to the right one.
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(ObjectUnit.Value), EngineeringUnits)))
            End If

            ' Raised even though the number itself is unchanged, so that listeners see the new
            ' unit; CovIncrement is passed as the sender.
            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub
    End Class

    ''' <summary>
    ''' Remote-temperature variant with the same members and behaviour as the illuminance class. It
    ''' differs in three ways: a base instance of 7004, a CovIncrement created without a unit, and
    ''' no default assigned to ObjectUnit.
    ''' </summary>
    <Serializable()> _
    <System.ComponentModel.Description("Multi Sensor Remote Temperature Object")> _
    <DefaultResourceMode(ResourceMode.MultipleIndexes Or ResourceMode.MultipleResources Or ResourceMode.SharingAllowed Or ResourceMode.InactiveAllowed Or ResourceMode.Dynamic)> _
    <FixedResourceQuantity(Integer.MaxValue)> _
    Public Class BacnetMultiSensorRemoteTemperatureObjectResource

        Inherits BacnetObjectResource

        ''' <summary>
        ''' Index 0 maps to 7004 and index 1 to 7104. Because 7002 and 7004 differ by 2 while both
        ''' step by 100, the two classes can never produce the same instance number.
        ''' </summary>
        Private Const ObjectInstanceIdOffset = 7004
        Private Const IndexOffsetMultiplier = 100

        Public Overrides ReadOnly Property ObjectName As StringProperty
            Get
                Return Properties.Item("ObjectName")
            End Get
        End Property
        Public ReadOnly Property ObjectUnit As ScalarProperty
            Get
                Return Properties.Item("ObjectUnit")
            End Get
        End Property
        Public ReadOnly Property CovPeriod As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovPeriod")
            End Get
        End Property
        Public ReadOnly Property CovMinSendTime As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovMinSendTime")
            End Get
        End Property
        Public ReadOnly Property CovIncrement As ScalarWithUnitsProperty
            Get
                Return Properties.Item("CovIncrement")
            End Get
        End Property

        Public Overrides ReadOnly Property ObjectType As ScalarProperty
            Get
                Return Properties.Item("ObjectType")
            End Get
        End Property

        Public Overrides ReadOnly Property Visible As BooleanProperty
            Get
                Return Properties.Item("Visible")
            End Get
        End Property

        ''' <summary>
        ''' Always Analog, so the identifier is always an AnalogInput.
        ''' </summary>
        Public Overrides Function GetObjectType() As BacnetObjectType
            Return BacnetObjectType.Analog
        End Function

        Public Sub New(ByVal index As Integer)
            MyBase.New(index)
        End Sub

        Protected Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
            MyBase.New(info, context)
        End Sub


        ''' <summary>
        ''' Same registration as the illuminance class, except that CovIncrement gets no initial
        ''' base unit here; UpdateCovIncrementUnit supplies one later.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            Properties.Add(New StringProperty(Me, "ObjectName", 32))
            Properties.Add(New ScalarProperty(Me, "ObjectUnit", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovPeriod", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovMinSendTime", ScalarPropertyType.UnsignedInteger16Bits, UnitsManager.GetUnit(EngineeringUnits.seconds)))
            Properties.Add(New ScalarWithUnitsProperty(Me, "CovIncrement", ScalarPropertyType.Real32Bits))
            Properties.Add(New ScalarProperty(Me, "ObjectType", ScalarPropertyType.UnsignedInteger8Bits))
            Properties.Add(New BooleanProperty(Me, "Visible"))

            ' Visible stays out of the binary stream; COV defaults are 5 s, 300 s and an increment
            ' of 1.
            Visible.IncludeInBinaryStream = False
            CovMinSendTime.Value = 5
            CovPeriod.Value = 300
            CovIncrement.Value = 1
            CovIncrement.FreezeUnits = True
            ' Save runs last so that the saved state holds these defaults.
            Save()
        End Sub


        Public Overrides Function GetDefaultNameToDisplay() As String
            ' Requires the source of the first relation to be a BacnetMultiSensorResource, because
            ' CType throws otherwise.
            If (GetRelationsAsTarget().Count > 0) Then
                Return CType(Me.GetRelationsAsTarget()(0).FromResource, BacnetMultiSensorResource).GetDefaultNameToDisplay()
            Else
                Return MyBase.GetDefaultNameToDisplay()
            End If
        End Function

        Public Overrides Function GetObjectIdentifier() As ObjectIdentifier
            Select Case Me.GetObjectType()
                ' Index 2 gives 7004 + 200 = 7204.
                Case BacnetObjectType.Binary : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.BinaryInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
                Case BacnetObjectType.MultiState : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.MultiStateInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
                Case Else : Return New ObjectIdentifier(Global.Braretix.Network.Data.Bacnet.ObjectType.AnalogInput, ObjectInstanceIdOffset + (CInt(Me.Index) * IndexOffsetMultiplier))
            End Select

        End Function

        Protected Overrides Sub OnResourcePropertyChanged(e As ResourcePropertyChangedEventArgs)
            MyBase.OnResourcePropertyChanged(e)

            ' Only a change to ObjectUnit re-derives the unit of the increment, after the base
            ' handler has run.
            If (e.Property Is ObjectUnit) Then
                UpdateCovIncrementUnit()
            End If
        End Sub

        Protected Overrides Sub OnAfterDeserialization(info As SerializationInfo)
            MyBase.OnAfterDeserialization(info)

            UpdateCovIncrementUnit()
        End Sub

        ''' <summary>
        ''' NoUnits clears the base units; any other value is resolved through UnitsManager.
        ''' </summary>
        Private Sub UpdateCovIncrementUnit()
            If (ObjectUnit.Value = EngineeringUnits.NoUnits) Then
                ' We need to flag the unit as dynamic to be able later to change it to the right one.
                CovIncrement.SetBaseUnits(Nothing)
            Else
                CovIncrement.SetBaseUnits(UnitsManager.GetUnit(CType(CInt(ObjectUnit.Value), EngineeringUnits)))
            End If

            ' Announces the unit change even though the value is the same.
            CovIncrement.NotifyValueChanged(CovIncrement, Nothing)
        End Sub
    End Class


End Namespace
