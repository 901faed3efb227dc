' Defines the data model for a BLE profile made of sections, services and characteristics, with an
' XML writer chosen for each type by attribute. DefaultSmartSenseBLEProfile creates its Write,
' Configuration and LiveData sections in InitializeProperties. The configuration section adds a
' single service, and each characteristic subclass fills its Value with a new instance of its
' structured payload type. DefaultSmartSenseBLEGlobalLiveData registers its named elements once,
' then exposes each one through a read-only property that looks the element up by the same string
' key. Every InitializeProperties override calls the base version first and Save last, so members
' the base class provides, such as Sections, are available before they are used.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.Properties

Namespace Model.Configuration.IP.SmartSense.Default

    ''' <summary>
    ''' Structured payload for the live-data characteristic; its element set is fixed in
    ''' InitializeProperties, and the shared BLEStructuredValueXmlWriter writes it to XML.
    ''' </summary>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BLEStructuredValueXmlWriter))>
    Public Class DefaultSmartSenseBLEGlobalLiveData
        Inherits BLEStructuredValue

#Region " Properties "

        ''' <summary>
        ''' Each getter returns the element registered under the same key string in
        ''' InitializeProperties, so the two strings must match exactly; renaming one without the
        ''' other leaves the getter looking up a key that was never added.
        ''' </summary>
        Public ReadOnly Property ActiveScenes As BLESignedInt32ValueElement
            Get
                ' The element type declared on the property must agree with the type constructed
                ' for this key, here a BLESignedInt32ValueElement.
                Return Me.Data.Value("ActiveScenes")
            End Get
        End Property

        Public ReadOnly Property Ecovue As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("Ecovue")
            End Get
        End Property

        Public ReadOnly Property HumidityValue As BLESignedInt16ValueElement
            Get
                Return Me.Data.Value("HumidityValue")
            End Get
        End Property


        Public ReadOnly Property CO2Value As BLESignedInt16ValueElement
            Get
                Return Me.Data.Value("CO2Value")
            End Get
        End Property

        Public ReadOnly Property HVACStatus As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("HVACStatus")
            End Get
        End Property


        ''' <summary>
        ''' Floating-point elements start as Single.NaN rather than zero, so a value that has never
        ''' been filled in can be told apart from a real reading of 0.0.
        ''' </summary>
        Public ReadOnly Property AmbientTemperature As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("AmbientTemperature")
            End Get
        End Property

        Public ReadOnly Property TemperatureSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("TemperatureSetpoint")
            End Get
        End Property

        ''' <summary>
        ''' Declared next to TemperatureSetpoint, but its element is added after RemoteStatusB in
        ''' InitializeProperties, so the order of these properties does not show the order of the
        ''' elements.
        ''' </summary>
        Public ReadOnly Property TemperatureSetpointFeedback As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("TemperatureSetpointFeedback")
            End Get
        End Property

        Public ReadOnly Property FanSpeed As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("FanSpeed")
            End Get
        End Property

        Public ReadOnly Property FanSpeedFeedback As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("FanSpeedFeedback")
            End Get
        End Property

        ''' <summary>
        ''' Like every signed integer element except ActiveScenes, Occupancy starts at -1.
        ''' </summary>
        Public ReadOnly Property Occupancy As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("Occupancy")
            End Get
        End Property

        Public ReadOnly Property RemoteAmbientTemperatureA As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("RemoteAmbientTemperatureA")
            End Get
        End Property

        Public ReadOnly Property RemoteAmbientTemperatureB As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("RemoteAmbientTemperatureB")
            End Get
        End Property

        Public ReadOnly Property RemoteHumidityA As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("RemoteHumidityA")
            End Get
        End Property

        Public ReadOnly Property RemoteHumidityB As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("RemoteHumidityB")
            End Get
        End Property

        Public ReadOnly Property RemoteStatusA As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("RemoteStatusA")
            End Get
        End Property

        Public ReadOnly Property RemoteStatusB As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("RemoteStatusB")
            End Get
        End Property

        Public ReadOnly Property HVACModeValue As BLESignedInt8ValueElement
            Get
                Return Me.Data.Value("HVACModeValue")
            End Get
        End Property


        Public ReadOnly Property OccupiedHeatingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("OccupiedHeatingSetpoint")
            End Get
        End Property

        Public ReadOnly Property OccupiedCoolingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("OccupiedCoolingSetpoint")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedHeatingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("UnoccupiedHeatingSetpoint")
            End Get
        End Property

        Public ReadOnly Property UnoccupiedCoolingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("UnoccupiedCoolingSetpoint")
            End Get
        End Property

        Public ReadOnly Property BypassHeatingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("BypassHeatingSetpoint")
            End Get
        End Property

        Public ReadOnly Property BypassCoolingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("BypassCoolingSetpoint")
            End Get
        End Property

        Public ReadOnly Property StandbyHeatingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("StandbyHeatingSetpoint")
            End Get
        End Property

        Public ReadOnly Property StandbyCoolingSetpoint As BLESingleFloatingPointValueElement
            Get
                Return Me.Data.Value("StandbyCoolingSetpoint")
            End Get
        End Property

#End Region

#Region " Constructors "

        ''' <summary>
        ''' A new instance gets its elements through the InitializeProperties override below, not
        ''' through this constructor, which only forwards to the base.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Serialization constructor: it only forwards to the base and adds no state of its own, so
        ''' restoring the elements is left to the base class.
        ''' </summary>
        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Builds the fixed set of 26 named elements in the order they are added. Each element's
        ''' width (signed 8, 16 or 32 bits, or single-precision float) matches the property that
        ''' reads it back; for example, HumidityValue is a 16-bit element here and a
        ''' BLESignedInt16ValueElement property above.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' ActiveScenes is the only element whose default is 0; every later signed integer
            ' element defaults to -1, and every floating-point element defaults to Single.NaN.
            Me.Data.Value.Add(New BLESignedInt32ValueElement("ActiveScenes", &H0, 0))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("Ecovue", &H0, -1))
            Me.Data.Value.Add(New BLESignedInt16ValueElement("HumidityValue", &H0, -1))
            Me.Data.Value.Add(New BLESignedInt16ValueElement("CO2Value", &H0, -1))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("HVACStatus", &H0, -1))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("AmbientTemperature", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("FanSpeed", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("FanSpeedFeedback", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("Occupancy", &H0, -1))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("RemoteAmbientTemperatureA", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("RemoteAmbientTemperatureB", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("RemoteHumidityA", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("RemoteHumidityB", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("RemoteStatusA", &H0, -1))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("RemoteStatusB", &H0, -1))
            ' This element is added out of step with the property list; moving an Add call changes
            ' where that element sits in the collection, and neither lookups nor the properties
            ' reveal that change.
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("TemperatureSetpointFeedback", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESignedInt8ValueElement("HVACModeValue", &H0, -1))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("OccupiedHeatingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("OccupiedCoolingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedHeatingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("UnoccupiedCoolingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("BypassHeatingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("BypassCoolingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("StandbyHeatingSetpoint", &H0, Single.NaN))
            Me.Data.Value.Add(New BLESingleFloatingPointValueElement("StandbyCoolingSetpoint", &H0, Single.NaN))
            ' Runs after all 26 Add calls, so the saved state holds the complete default element
            ' set.
            Me.Save()
        End Sub

#End Region


    End Class

    ''' <summary>
    ''' Characteristic whose value is a DefaultSmartSenseBLEGlobalLiveData payload; the shared
    ''' BLECharacteristicXmlWriter writes it, as it does the configuration characteristics below.
    ''' </summary>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLEGlobalLiveDataCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLEGlobalLiveData)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The name and id go straight to the base characteristic; this class does not check them.
        ''' </summary>
        Public Sub New(name As String, id As UInt32)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Each call installs a freshly constructed payload, so two characteristic instances never
        ''' share one live-data object.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            Me.Value.FastSetValue(New DefaultSmartSenseBLEGlobalLiveData())
            ' Save follows FastSetValue so that the recorded state already contains the payload.
            Me.Save()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Root profile, written under the XML element name SimpleProfile by its own profile writer
    ''' instead of a shared one.
    ''' </summary>
    <Braretix.Shared.Properties.XmlElementName("SimpleProfile")>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(DefaultSmartSenseBLEProfileXmlWriter))>
    Public Class DefaultSmartSenseBLEProfile
        Inherits BLEProfile

#Region " Properties "

        ''' <summary>
        ''' Overridable, unlike the section getters. The cast succeeds only while the "Capabilities"
        ''' entry holds the GenericProperty(Of DefaultSmartSenseBLESimpleProfileCapabilities)
        ''' inserted in InitializeProperties.
        ''' </summary>
        Public Overridable ReadOnly Property Capabilities As GenericProperty(Of DefaultSmartSenseBLESimpleProfileCapabilities)
            Get
                Return CType(Me.Properties("Capabilities"), GenericProperty(Of DefaultSmartSenseBLESimpleProfileCapabilities))
            End Get
        End Property

        ''' <summary>
        ''' Sections are fetched by key and cast with CType; if the entry under "Write" were
        ''' replaced with an object of another type, the cast would throw InvalidCastException.
        ''' </summary>
        Public ReadOnly Property WriteSection As DefaultSmartSenseBLEWriteSection
            Get
                Return CType(Me.Sections.Value("Write"), DefaultSmartSenseBLEWriteSection)
            End Get
        End Property

        Public ReadOnly Property ConfigurationSection As DefaultSmartSenseBLEConfigurationSection
            Get
                Return CType(Me.Sections.Value("Configuration"), DefaultSmartSenseBLEConfigurationSection)
            End Get
        End Property

        Public ReadOnly Property LiveDataSection As DefaultSmartSenseBLELiveDataSection
            Get
                Return CType(Me.Sections.Value("LiveData"), DefaultSmartSenseBLELiveDataSection)
            End Get
        End Property

#End Region 'Properties

#Region " Initialization "

        ''' <summary>
        ''' The parameterless form passes String.Empty as the profile name.
        ''' </summary>
        Public Sub New()
            MyBase.New(String.Empty)
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region 'Initialization

#Region " Methods "

        ''' <summary>
        ''' The base runs first so that Sections exists and can be located and filled; the
        ''' capabilities property and the three sections are added after it.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Capabilities is inserted at the current index of Sections, which moves Sections one
            ' place later, so Capabilities sits directly before it in the property list. For
            ' example, if Sections was at index 3, Capabilities takes index 3 and Sections moves
            ' to 4.
            Me.InsertProperty(Me.IndexOfProperty(Me.Sections), New GenericProperty(Of DefaultSmartSenseBLESimpleProfileCapabilities)(Me, "Capabilities", New DefaultSmartSenseBLESimpleProfileCapabilities))

            ' The three names added here are the keys read by the WriteSection,
            ' ConfigurationSection and LiveDataSection getters; the order of these Add calls sets
            ' the order of the sections in the collection.
            Me.Sections.Value.Add(New DefaultSmartSenseBLEWriteSection("Write"))
            Me.Sections.Value.Add(New DefaultSmartSenseBLEConfigurationSection("Configuration"))
            Me.Sections.Value.Add(New DefaultSmartSenseBLELiveDataSection("LiveData"))

            ' Save runs only once the capabilities property and all three sections are in place.
            Me.Save()
        End Sub

#End Region

    End Class

#Region " Configuration "

    ''' <summary>
    ''' Configuration section of the profile, written under the XML name ConfigurationSection by its
    ''' own section writer.
    ''' </summary>
    <Braretix.Shared.Properties.XmlElementName("ConfigurationSection")>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(DefaultSmartSenseBLEConfigurationSectionXmlWriter))>
    Public Class DefaultSmartSenseBLEConfigurationSection
        Inherits BLEProfileSection

#Region " Properties "

        ''' <summary>
        ''' Returns the service that InitializeProperties adds under the key "Configuration", cast
        ''' to its concrete type.
        ''' </summary>
        Public ReadOnly Property ConfigurationService As DefaultSmartSenseBLEConfigurationService
            Get
                Return CType(Me.Services.Value("Configuration"), DefaultSmartSenseBLEConfigurationService)
            End Get
        End Property

#End Region

#Region " Initialization "

        ''' <summary>
        ''' As in the profile, the parameterless form passes String.Empty as the name; the profile
        ''' itself uses the named form with "Configuration".
        ''' </summary>
        Public Sub New()
            MyBase.New(String.Empty)
        End Sub

        Public Sub New(name As String)
            MyBase.New(name)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' The base runs first so that Services exists before the single configuration service is
        ''' added to it.
        ''' </summary>
        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' The service shares the name "Configuration" with its section but is a separate
            ' object; the getter above depends on this key, and &H1 is passed as the second
            ' constructor argument.
            Me.Services.Value.Add(New DefaultSmartSenseBLEConfigurationService("Configuration", &H1))
            Me.Save()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Characteristic holding a DefaultSmartSenseBLEGlobalConfiguration payload, built with the
    ''' same pattern as the live-data characteristic.
    ''' </summary>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLEGlobalConfigurationCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLEGlobalConfiguration)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String, id As UInt32)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Installs a new payload for each characteristic instance before Save records the
            ' state.
            Me.Value.FastSetValue(New DefaultSmartSenseBLEGlobalConfiguration())
            Me.Save()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Same construction pattern, here carrying a DefaultSmartSenseBLELightGroupsConfiguration
    ''' payload.
    ''' </summary>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLELightGroupsConfigurationCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLELightGroupsConfiguration)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String, id As UInt32)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Each instance gets its own light-groups payload object; none is shared between
            ' characteristics.
            Me.Value.FastSetValue(New DefaultSmartSenseBLELightGroupsConfiguration())
            Me.Save()
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Same construction pattern, carrying a DefaultSmartSenseBLESunblindGroupsConfiguration
    ''' payload.
    ''' </summary>
    <Braretix.Shared.ObjectWrite.Xml.ObjectXmlWriter(GetType(BLECharacteristicXmlWriter))>
    Public Class DefaultSmartSenseBLESunblindGroupsConfigurationCharacteristic
        Inherits BLECharacteristic(Of DefaultSmartSenseBLESunblindGroupsConfiguration)

#Region " Constructors "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(name As String, id As UInt32)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

#End Region

#Region " Methods "

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()
            ' Each instance gets its own sunblind-groups payload, installed before Save in the
            ' same order as the other characteristics.
            Me.Value.FastSetValue(New DefaultSmartSenseBLESunblindGroupsConfiguration())
            Me.Save()
        End Sub

#End Region

    End Class

#End Region

End Namespace
