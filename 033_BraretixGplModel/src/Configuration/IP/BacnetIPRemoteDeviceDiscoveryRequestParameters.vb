' Holds the parameters of a remote device discovery request as a component written to XML as a
' Discovery element by ComponentXmlWriter. Each setting is a typed property created in
' InitializeProperties and fetched by key, with display name, default, range and XML attributes
' declared on its getter. OnPropertyChanged keeps dependent properties in step: turning the
' instance range on or off updates the XML visibility and operational state of both limits, and
' changing the network mode sets the network address for the fixed modes and updates its
' operational attribute.
Imports System.ComponentModel
Imports Braretix.Network.Data.Units
Imports Braretix.Network.Data
Imports Braretix.Shared.Properties
Imports Braretix.Shared.Xml
Imports Braretix.Shared.ObjectWrite.Xml
Imports Braretix.Shared.ObjectRead.Xml

Namespace Configuration.IP
    <XmlElementName("Discovery")>
    <ObjectXmlWriter(GetType(ComponentXmlWriter))>
    Public Class BacnetIPRemoteDeviceDiscoveryRequestParameters
        Inherits Braretix.Shared.Properties.Component

        ''' <summary>
        ''' DiscoveryNetworkMode carries XmlVisible(False), so the chosen mode reaches the XML only
        ''' through the NetworkAddress value that AdjustNetworkMode sets.
        ''' </summary>
        Enum NetworkMode
            <Description("Local")>
            Local = 0
            <Description("Broadcast")>
            Broadcast
            <Description("Specific")>
            Specific
        End Enum

        <OperationalAttribute(False, PropertyOperationState.DisplayedReadOnly)>
        <XmlVisible(False)>
        Public Overrides ReadOnly Property Name As GenericProperty(Of String)
            Get
                Return MyBase.Name
            End Get
        End Property

        <DisplayName("Clear Device Cache")>
        <DefaultValue(False)>
        <XmlElementName("clearCache")>
        Public ReadOnly Property ClearCache As GenericProperty(Of Boolean)
            Get
                Return Properties("ClearCache")
            End Get
        End Property

        ''' <summary>
        ''' This flag is not written to XML itself; it only controls whether the two limits are.
        ''' </summary>
        <DisplayName("Use Device Instance Range")>
        <DefaultValue(False)>
        <XmlVisible(False)>
        Public ReadOnly Property UseDeviceInstanceRange As GenericProperty(Of Boolean)
            Get
                Return Properties("UseDeviceInstanceRange")
            End Get
        End Property

        ''' <summary>
        ''' Both limits share the range 0 to 4194302; they start hidden from XML and invisible, and
        ''' only AdjustDeviceInstanceRangeLimitAttributes changes that.
        ''' </summary>
        <DisplayName("Device Instance Range Low Limit")>
        <DefaultValue(0)>
        <Braretix.Shared.Properties.Range(0, 4194302)>
        <XmlElementName("deviceInstanceRangeLowLimit")>
        <XmlVisible(False)>
        <OperationalAttribute(False, PropertyOperationState.InvisibleAndReadOnly)>
        Public ReadOnly Property DeviceInstanceRangeLowLimit As GenericProperty(Of Integer)
            Get
                Return Properties("DeviceInstanceRangeLowLimit")
            End Get
        End Property

        <DisplayName("Device Instance Range High Limit")>
        <DefaultValue(4194302)>
        <Braretix.Shared.Properties.Range(0, 4194302)>
        <XmlElementName("deviceInstanceRangeHighLimit")>
        <XmlVisible(False)>
        <OperationalAttribute(False, PropertyOperationState.InvisibleAndReadOnly)>
        Public ReadOnly Property DeviceInstanceRangeHighLimit As GenericProperty(Of Integer)
            Get
                Return Properties("DeviceInstanceRangeHighLimit")
            End Get
        End Property

        <DisplayName("Network")>
        <XmlVisible(False)>
        <DefaultValue(NetworkMode.Broadcast)>
        Public ReadOnly Property DiscoveryNetworkMode As GenericProperty(Of NetworkMode)
            Get
                Return Properties("DiscoveryNetworkMode")
            End Get
        End Property

        ''' <summary>
        ''' Valid addresses run from 0 to 65535, the two ends being the values AdjustNetworkMode
        ''' sets for Local and Broadcast.
        ''' </summary>
        <DisplayName("Network Address")>
        <DefaultValue(65535)>
        <Braretix.Shared.Properties.Range(0, 65535)>
        <XmlElementName("networkAddress")>
        <OperationalAttribute(False, PropertyOperationState.InvisibleAndReadOnly)>
        Public ReadOnly Property NetworkAddress As GenericProperty(Of Integer)
            Get
                Return Properties("NetworkAddress")
            End Get
        End Property

        ''' <summary>
        ''' Timeout is in milliseconds with a range of 10000 to 120000, that is 10 to 120 seconds.
        ''' </summary>
        <DisplayName("Timeout")>
        <DefaultValue(10000)>
        <Braretix.Shared.Properties.Range(10000, 120000)>
        <XmlElementName("timeout")>
        Public ReadOnly Property Timeout As PropertyWithUnits(Of Integer)
            Get
                Return Properties("Timeout")
            End Get
        End Property

        Protected Overrides Sub InitializeProperties()
            MyBase.InitializeProperties()

            ' Name gets a fixed value and is saved at once, before any of the setting properties
            ' exist.
            Name.Value = "Discovery Parameters"
            Name.Save()

            AddProperty(New GenericProperty(Of Boolean)(Me, "ClearCache"))
            AddProperty(New GenericProperty(Of Boolean)(Me, "UseDeviceInstanceRange"))
            AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstanceRangeLowLimit"))
            AddProperty(New GenericProperty(Of Integer)(Me, "DeviceInstanceRangeHighLimit"))
            AddProperty(New GenericProperty(Of NetworkMode)(Me, "DiscoveryNetworkMode"))
            AddProperty(New GenericProperty(Of Integer)(Me, "NetworkAddress"))

            ' Timeout is created with milliseconds, and its Units are set to the milliseconds unit
            ' from UnitsManager before FreezeUnits is turned on.
            AddProperty(New PropertyWithUnits(Of Integer)(Me, "Timeout", EngineeringUnits.Milliseconds))
            Timeout.Units = UnitsManager.GetUnit(EngineeringUnits.Milliseconds)
            Timeout.FreezeUnits = True
        End Sub

        ''' <summary>
        ''' Only UseDeviceInstanceRange and DiscoveryNetworkMode trigger adjustments; every change,
        ''' including those two, still reaches the base handler afterwards.
        ''' </summary>
        Protected Overrides Sub OnPropertyChanged(e As PropertyValueChangedEventArgs)
            If e.Property Is UseDeviceInstanceRange Then
                AdjustDeviceInstanceRangeLimitAttributes()
            ElseIf e.Property Is DiscoveryNetworkMode Then
                AdjustNetworkMode()
            End If

            MyBase.OnPropertyChanged(e)
        End Sub

        ''' <summary>
        ''' The attributes added here are rebuilt from the current flag each time: with the flag on,
        ''' both limits become XML-visible with Normal state; with it off, they are hidden from XML
        ''' and InvisibleAndReadOnly.
        ''' </summary>
        Private Sub AdjustDeviceInstanceRangeLimitAttributes()
            DeviceInstanceRangeHighLimit.AddAttribute(New XmlVisibleAttribute(UseDeviceInstanceRange.Value))
            DeviceInstanceRangeHighLimit.AddAttribute(New OperationalAttribute(UseDeviceInstanceRange.Value,
                                                                        If(UseDeviceInstanceRange.Value, PropertyOperationState.Normal, PropertyOperationState.InvisibleAndReadOnly)))

            DeviceInstanceRangeLowLimit.AddAttribute(New XmlVisibleAttribute(UseDeviceInstanceRange.Value))
            DeviceInstanceRangeLowLimit.AddAttribute(New OperationalAttribute(UseDeviceInstanceRange.Value,
                                                                       If(UseDeviceInstanceRange.Value, PropertyOperationState.Normal, PropertyOperationState.InvisibleAndReadOnly)))
        End Sub

        ''' <summary>
        ''' Broadcast forces the address to 65535 and Local to 0; Specific keeps whatever address
        ''' was entered. The operational attribute's flag is true only in Specific mode.
        ''' </summary>
        Private Sub AdjustNetworkMode()
            If DiscoveryNetworkMode.Value = NetworkMode.Broadcast Then
                NetworkAddress.Value = 65535
            ElseIf DiscoveryNetworkMode.Value = NetworkMode.Local Then
                NetworkAddress.Value = 0
            End If
            NetworkAddress.AddAttribute(New OperationalAttribute(DiscoveryNetworkMode.Value = NetworkMode.Specific,
                                                                 PropertyOperationState.InvisibleAndReadOnly))
        End Sub
    End Class
End Namespace
