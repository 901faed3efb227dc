' Defines four configuration wrappers for SmartSense default applications. Each builds a fixed set
' of named BLE value elements in InitializeProperties and exposes them through read-only
' properties that look each element up by name and cast it to its concrete type. Two classes
' derive from BLEXmlBinaryValue and keep their elements in Data.Value: the global settings with a
' schedule list, and a wrapper holding one light group list. The other two derive from
' BLEGroupElement, keep elements in Elements.Value, and share a five-slot layout for a light group
' and a sunblind group. In every InitializeProperties the base initialization runs first, then the
' elements are added, and Save is called last.
Imports Braretix.Gpl.SmartSense.Layout.Model
Imports Braretix.Gpl.Model.Configuration.EnOcean
Imports Braretix.Gpl.Model.Resources
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.Properties
Namespace Model.Configuration.IP.SmartSense.Default
''' <summary>Wraps the BLE Global Configuration XML binary value for SmartSense default applications.</summary>  
<ObjectXmlWriter(GetType(BLEXmlBinaryValueXmlWriter))>
Public Class DefaultSmartSenseBLEGlobalConfiguration
    Inherits BLEXmlBinaryValue

#Region "Properties"
    ''' <summary>
    ''' Every property in this region reads Data.Value by a string key and casts with CType. The key
    ''' and the element type must match the Add call in InitializeProperties, because CType throws
    ''' InvalidCastException when the stored element is of another type.
    ''' </summary>
    Public ReadOnly Property TemperatureUnit As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("TemperatureUnit"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureMinimumSetpoint As BLESingleFloatingPointValueElement
        Get
            Return CType(Me.Data.Value("TemperatureMinimumSetpoint"), BLESingleFloatingPointValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureMaximumSetpoint As BLESingleFloatingPointValueElement
        Get
            Return CType(Me.Data.Value("TemperatureMaximumSetpoint"), BLESingleFloatingPointValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureSetpointStep As BLESingleFloatingPointValueElement
        Get
            Return CType(Me.Data.Value("TemperatureSetpointStep"), BLESingleFloatingPointValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureDisplayPrecision As BLESingleFloatingPointValueElement
        Get
            Return CType(Me.Data.Value("TemperatureDisplayPrecision"), BLESingleFloatingPointValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureIsRelative As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("TemperatureIsRelative"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property HasGlobalLightControls As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasGlobalLightControls"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property FanStepCount As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("FanStepCount"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property FanHasAuto As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("FanHasAuto"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property GlobalBlindRotationMode As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("GlobalBlindRotationMode"), BLESignedVariableIntValueElement)
        End Get
    End Property

    ''' <summary>
    ''' HasCO2 is listed before HasHumidity here, but the numbers come from InitializeProperties,
    ''' where HasHumidity takes 11 and HasCO2 takes 12. Reordering properties has no effect on the
    ''' numbering.
    ''' </summary>
    Public ReadOnly Property HasCO2 As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasCO2"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property HasHumidity As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasHumidity"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property HasAmbientTemperature As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasAmbientTemperature"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property HasEcoVue As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasEcoVue"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property UseInternalSensorsOnRemoteControl As BLEUnsignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("UseInternalSensorsOnRemoteControl"), BLEUnsignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property BLEUpdateRate As BLEUnsignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("BLEUpdateRate"), BLEUnsignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property GlobalCapabilities As BLEUnsignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("GlobalCapabilities"), BLEUnsignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property HasOccupancy As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasOccupancy"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property HasHVACMode As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("HasHVACMode"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property MenuSettings As BLEUnsignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("MenuSettings"), BLEUnsignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property TemperatureSetpointHasAuto As BLEBooleanValueElement
        Get
            Return CType(Me.Data.Value("TemperatureSetpointHasAuto"), BLEBooleanValueElement)
        End Get
    End Property

    ''' <summary>
    ''' The key is "ScheduleCollection", not the property name, so renaming the key here or in the
    ''' Add call alone breaks the lookup.
    ''' </summary>
    Public ReadOnly Property Schedules As BLEListElement
        Get
            Return CType(Me.Data.Value("ScheduleCollection"), BLEListElement)
        End Get
    End Property

    Public ReadOnly Property HVACModeFilter As BLEUnsignedVariableIntValueElement
        Get
            Return CType(Me.Data.Value("HVACModeFilter"), BLEUnsignedVariableIntValueElement)
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Delegates entirely to the base constructor; the element set is defined by the
    ''' InitializeProperties override, not here.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This is the deserialization constructor of the standard ISerializable pattern: the runtime
    ''' calls it with the stored SerializationInfo, and it passes both arguments unchanged to the
    ''' base class.
    ''' </summary>
    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Values initialization"
    ''' <summary>
    ''' Builds the global settings table, with MyBase.InitializeProperties running before any Add so
    ''' the base class's own setup comes first.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' Each element gets a name, used by the properties as a lookup key, and a distinct number
        ' that rises from 1 to 25. Signed integers get -1 or 0 as their third argument, unsigned
        ' ones 0, and booleans False.
        Me.Data.Value.Add(New BLESignedVariableIntValueElement("TemperatureUnit", 1, -1))
        ' The four floating-point elements get Single.NaN as their third argument. Code comparing
        ' such a value must use Single.IsNaN, since NaN compares unequal to everything, itself
        ' included.
        Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureMinimumSetpoint", 2, Single.NaN))
        Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureMaximumSetpoint", 3, Single.NaN))
        Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureSetpointStep", 4, Single.NaN))
        Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureDisplayPrecision", 5, Single.NaN))
        Me.Data.Value.Add(New BLESignedVariableIntValueElement("TemperatureIsRelative", 6, -1))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasGlobalLightControls", 7, False))
        Me.Data.Value.Add(New BLESignedVariableIntValueElement("FanStepCount", 8, -1))
        Me.Data.Value.Add(New BLEBooleanValueElement("FanHasAuto", 9, False))
        ' Unlike the other signed integers here, GlobalBlindRotationMode gets 0 rather than -1 as
        ' its third argument.
        Me.Data.Value.Add(New BLESignedVariableIntValueElement("GlobalBlindRotationMode", 10, 0))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasHumidity", 11, False))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasCO2", 12, False))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasAmbientTemperature", 13, False))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasEcoVue", 14, False))
        Me.Data.Value.Add(New BLEUnsignedVariableIntValueElement("UseInternalSensorsOnRemoteControl", 15, 0))
        Me.Data.Value.Add(New BLEUnsignedVariableIntValueElement("BLEUpdateRate", 16, 0))
        Me.Data.Value.Add(New BLEUnsignedVariableIntValueElement("GlobalCapabilities", 17, 0))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasOccupancy", 18, False))
        Me.Data.Value.Add(New BLEBooleanValueElement("HasHVACMode", 19, False))
        Me.Data.Value.Add(New BLEUnsignedVariableIntValueElement("MenuSettings", 20, 0))
        ' Elements 21 and 22 are useless
        Me.Data.Value.Add(New BLEBooleanValueElement("TemperatureSetpointHasAuto", 23, False))
        ' The Small collection size representation is set in the object initializer, so it is
        ' already in place when the list enters Data.Value.
        Me.Data.Value.Add(New BLEListElement("ScheduleCollection", 24) With {.ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.Small})
        ' HVACModeFilter takes 25, directly after the list at 24, so numbering continues past the
        ' collection without a further gap.
        Me.Data.Value.Add(New BLEUnsignedVariableIntValueElement("HVACModeFilter", 25, 0))

        ' Save runs only after all 23 elements are in Data.Value.
        Me.Save()
    End Sub
#End Region

End Class

''' <summary>Wraps the BLE Light Group Configuration Group for SmartSense default applications.</summary>  
<ObjectXmlWriter(GetType(Common.BLE.BLEGroupElementXmlWriter))>
Public Class DefaultSmartSenseBLELightGroupConfiguration
    Inherits BLEGroupElement

#Region "Properties"
    ''' <summary>
    ''' These properties read Elements.Value rather than Data.Value, because this class derives from
    ''' BLEGroupElement. Again, the key and cast type must match the Add call.
    ''' </summary>
    Public ReadOnly Property Index As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Elements.Value("Index"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property DisplayName As BLEStringValueElement
        Get
            Return CType(Me.Elements.Value("DisplayName"), BLEStringValueElement)
        End Get
    End Property

    Public ReadOnly Property Capabilities As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Elements.Value("Capabilities"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property HasAuto As BLEBooleanValueElement
        Get
            Return CType(Me.Elements.Value("HasAuto"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property Enabled As BLEBooleanValueElement
        Get
            Return CType(Me.Elements.Value("Enabled"), BLEBooleanValueElement)
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Passes the group name "LightGroup" and the number 1 to BLEGroupElement; the sunblind class
    ''' passes "BlindGroup" with the same number.
    ''' </summary>
    Public Sub New()
        MyBase.New("LightGroup", 1)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Values initialization"
    ''' <summary>
    ''' Adds five elements numbered 0 to 4, whereas the global configuration starts its numbering at
    ''' 1. Index is the only one given -1.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.Elements.Value.Add(New BLESignedVariableIntValueElement("Index", 0, -1))
        Me.Elements.Value.Add(New BLEStringValueElement("DisplayName", 1, String.Empty))
        Me.Elements.Value.Add(New BLESignedVariableIntValueElement("Capabilities", 2, 0))
        Me.Elements.Value.Add(New BLEBooleanValueElement("HasAuto", 3, False))
        Me.Elements.Value.Add(New BLEBooleanValueElement("Enabled", 4, False))

        ' Goes through the DisplayName property, which looks up the element added just above, so
        ' this line must stay after the Adds. It attaches a maximum length of 14 to the string
        ' value.
        DisplayName.Value.AddAttribute(New MaxLengthAttribute(14))

        ' Save comes last, after the elements and the length attribute are in place.
        Me.Save()
    End Sub
#End Region

End Class

''' <summary>Wraps the BLE Ligth Groups Configuration XML binary value for SmartSense default applications.</summary>  
<ObjectXmlWriter(GetType(BLEXmlBinaryValueXmlWriter))>
Public Class DefaultSmartSenseBLELightGroupsConfiguration
    Inherits BLEXmlBinaryValue

#Region "Properties"
    ''' <summary>
    ''' Reads the list under the key "LightGroupCollection", which differs from the property name;
    ''' both strings must change together.
    ''' </summary>
    Public ReadOnly Property Groups As BLEListElement
        Get
            Return CType(Me.Data.Value("LightGroupCollection"), BLEListElement)
        End Get
    End Property

#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Values initialization"
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        ' This is the wrapper's only element. It carries the number 15 and, like the schedule
        ' list, has the Small size representation set before it is added.
        Me.Data.Value.Add(New BLEListElement("LightGroupCollection", 15) With {.ElementsBinarySizeRepresentation = BLEBinaryCollectionSizeRepresentation.Small})

        ' Save follows the single Add, in the same order as the other classes.
        Me.Save()
    End Sub
#End Region

End Class

''' <summary>Wraps the BLE Sunblind Group Configuration Group for SmartSense default applications.</summary>  
<ObjectXmlWriter(GetType(Common.BLE.BLEGroupElementXmlWriter))>
Public Class DefaultSmartSenseBLESunblindGroupConfiguration
    Inherits BLEGroupElement

#Region "Properties"
    Public ReadOnly Property Index As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Elements.Value("Index"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property DisplayName As BLEStringValueElement
        Get
            Return CType(Me.Elements.Value("DisplayName"), BLEStringValueElement)
        End Get
    End Property

    ''' <summary>
    ''' RotationMode sits at number 2, the slot the light group uses for Capabilities; both are
    ''' signed integers.
    ''' </summary>
    Public ReadOnly Property RotationMode As BLESignedVariableIntValueElement
        Get
            Return CType(Me.Elements.Value("RotationMode"), BLESignedVariableIntValueElement)
        End Get
    End Property

    Public ReadOnly Property HasAuto As BLEBooleanValueElement
        Get
            Return CType(Me.Elements.Value("HasAuto"), BLEBooleanValueElement)
        End Get
    End Property

    Public ReadOnly Property Enabled As BLEBooleanValueElement
        Get
            Return CType(Me.Elements.Value("Enabled"), BLEBooleanValueElement)
        End Get
    End Property

#End Region

#Region "Constructors"
    ''' <summary>
    ''' Passes "BlindGroup" and 1 to BLEGroupElement, mirroring the light group constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New("BlindGroup", 1)
    End Sub

    Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        MyBase.New(info, context)
    End Sub

#End Region

#Region "Values initialization"
    ''' <summary>
    ''' Same layout as the light group: Index, DisplayName, a signed integer at 2, then HasAuto and
    ''' Enabled. Only the element at 2 differs, and it is added with 0.
    ''' </summary>
    Protected Overrides Sub InitializeProperties()
        MyBase.InitializeProperties()

        Me.Elements.Value.Add(New BLESignedVariableIntValueElement("Index", 0, -1))
        Me.Elements.Value.Add(New BLEStringValueElement("DisplayName", 1, String.Empty))
        Me.Elements.Value.Add(New BLESignedVariableIntValueElement("RotationMode", 2, 0))
        Me.Elements.Value.Add(New BLEBooleanValueElement("HasAuto", 3, False))
        Me.Elements.Value.Add(New BLEBooleanValueElement("Enabled", 4, False))

        ' Same 14-character cap as the light group name, and it likewise depends on the
        ' DisplayName element already being in Elements.Value.
        DisplayName.Value.AddAttribute(New MaxLengthAttribute(14))

        ' Save runs after all five elements and the attribute are in place.
        Me.Save()
    End Sub
#End Region

End Class
End Namespace
