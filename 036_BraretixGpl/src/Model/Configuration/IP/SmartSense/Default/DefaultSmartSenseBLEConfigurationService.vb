' Builds a read-only BLE service holding four configuration characteristics: global, light groups,
' sunblind groups and custom actions. InitializeProperties registers them under fixed names with
' ids 0 to 3 and then sets each one's property flags to Read. The typed properties fetch them back
' from Characteristics by those same names. XML output goes through BLEServiceXmlWriter, as named
' in the attribute.
Imports Braretix.Gpl.Model.Configuration.Common.BLE
Imports Braretix.Shared.ObjectWrite.Xml

Namespace Model.Configuration.IP.SmartSense.Default
    <ObjectXmlWriter(GetType(BLEServiceXmlWriter))>
    Public Class DefaultSmartSenseBLEConfigurationService
        Inherits BLEService

#Region " Public Properties "

        Public ReadOnly Property GlobalConfigurationCharacteristic() As DefaultSmartSenseBLEGlobalConfigurationCharacteristic
            Get
                ' Looks the characteristic up by the name registered in InitializeProperties, so
                ' renaming only one side makes this lookup miss.
                Return Characteristics.Value("GlobalConfiguration")
            End Get
        End Property

        Public ReadOnly Property LightGroupsConfigurationCharacteristic() As DefaultSmartSenseBLELightGroupsConfigurationCharacteristic
            Get
                ' The key is the singular 'LightGroupConfiguration', matching the Add call, not
                ' the plural property name.
                Return Characteristics.Value("LightGroupConfiguration")
            End Get
        End Property

        Public ReadOnly Property SunblindGroupsConfigurationCharacteristic() As DefaultSmartSenseBLESunblindGroupsConfigurationCharacteristic
            Get
                ' The key uses 'Blind', as registered below, although the property and its type
                ' say Sunblind.
                Return Characteristics.Value("BlindGroupConfiguration")
            End Get
        End Property

        Public ReadOnly Property CustomActionsConfigurationCharacteristic() As DefaultSmartSenseBLECustomActionsConfigurationCharacteristic
            Get
                Return Characteristics.Value("CustomActionConfiguration")
            End Get
        End Property

#End Region ' Public Properties

#Region " Construction "

        Public Sub New()

        End Sub

        Public Sub New(ByVal name As String, ByVal id As UInteger)
            MyBase.New(name, id)
        End Sub

        Protected Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As System.Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' All characteristics are added before any flag is set, because the typed properties
            ' used below read them back by name; ids 0, 1, 2 and 3 follow the order of these
            ' calls.
            Me.Characteristics.Value.Add(New DefaultSmartSenseBLEGlobalConfigurationCharacteristic("GlobalConfiguration", 0))
            Me.Characteristics.Value.Add(New DefaultSmartSenseBLELightGroupsConfigurationCharacteristic("LightGroupConfiguration", 1))
            Me.Characteristics.Value.Add(New DefaultSmartSenseBLESunblindGroupsConfigurationCharacteristic("BlindGroupConfiguration", 2))
            Me.Characteristics.Value.Add(New DefaultSmartSenseBLECustomActionsConfigurationCharacteristic("CustomActionConfiguration", 3))

            ' Each assignment replaces the flags with Read alone rather than adding Read to
            ' existing flags.
            GlobalConfigurationCharacteristic.PropertyFlags.Value = BLECharacteristicPropertyFlags.Read
            LightGroupsConfigurationCharacteristic.PropertyFlags.Value = BLECharacteristicPropertyFlags.Read
            SunblindGroupsConfigurationCharacteristic.PropertyFlags.Value = BLECharacteristicPropertyFlags.Read
            CustomActionsConfigurationCharacteristic.PropertyFlags.Value = BLECharacteristicPropertyFlags.Read

            ' Save runs last, so it sees all four characteristics with their flags already in
            ' place.
            Save()
        End Sub

#End Region ' Construction 

    End Class

End Namespace
