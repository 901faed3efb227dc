' Supplies the JSON attributes that shape how SmartSense configuration resources are serialized.
' The inherited attributes are gathered first. The remote humidity, RSSI, status and temperature
' values for A and B are then hidden, and eight settings get kebab-case JSON names. The two
' wireless room sensor flags are placed under the "wireless-room-sensor" path with names of their
' own. Attributes are keyed by property instance, so these extra entries apply only when the
' container is a SmartSenseConfigurationResource; any other container keeps only the base
' attributes.
Imports System.Reflection
Imports Braretix.Gpl.Model.Configuration.IP.SmartSense
Imports Braretix.Shared.Properties

Namespace Configuration.Synchronization.SmartSense.IP2
''' <summary>
''' This class provides the JSON attributes used to serialize IP2 Smartsense configuration resource to a device configuration file.
''' </summary>
Public Class IPSmartSenseConfigurationResourceJsonAttributeProvider
    Inherits Configuration.IP2.Synchronization.IPResourceJsonAttributeProvider

    ''' <summary>
    ''' Shared path segment that nests both sensor-source properties under one JSON object.
    ''' </summary>
    Private Const WirelessRoomSensorPath As String = "wireless-room-sensor"

    ''' <summary>
    ''' Accepts SmartSenseConfigurationResource and any type derived from it.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As System.Type) As Boolean
        Return GetType(SmartSenseConfigurationResource).IsAssignableFrom(objectType)
    End Function

    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' The base attributes are collected into the dictionary before the SmartSense-specific
        ' entries are added.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)
        Dim resource As SmartSenseConfigurationResource

        ' TryCast yields Nothing for other container types, which then keep only the base
        ' attributes.
        resource = TryCast(container, SmartSenseConfigurationResource)
        If resource IsNot Nothing Then
            '' Not used in 3.0 configuration
            propertyAttributes.AddAttribute(resource.SystemRemoteHumidityAValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteHumidityBValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteRSSIAValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteRSSIBValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteStatusAValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteStatusBValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteTemperatureAValue, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(resource.SystemRemoteTemperatureBValue, New JsonVisibleAttribute(False))

            ' The JSON names differ from the property names; for example, Languages is written as
            ' "available-languages" and ObjectName as "name".
            propertyAttributes.AddAttribute(resource.Languages, New JsonPropertyNameAttribute("available-languages"))
            propertyAttributes.AddAttribute(resource.BLETimeout, New JsonPropertyNameAttribute("ble-timeout"))
            propertyAttributes.AddAttribute(resource.DefaultLanguage, New JsonPropertyNameAttribute("default-language"))
            propertyAttributes.AddAttribute(resource.EditionTimeout, New JsonPropertyNameAttribute("edition-timeout"))
            propertyAttributes.AddAttribute(resource.ObjectName, New JsonPropertyNameAttribute("name"))
            propertyAttributes.AddAttribute(resource.SessionTimeout, New JsonPropertyNameAttribute("session-timeout"))
            propertyAttributes.AddAttribute(resource.ScreenTimeout, New JsonPropertyNameAttribute("screen-timeout"))
            propertyAttributes.AddAttribute(resource.RollingTimeout, New JsonPropertyNameAttribute("rolling-timeout"))

            '' new properties 
            Me.GetWirelessRoomSensorPropertiesAttributes(resource, propertyAttributes)

        End If
    End Sub

#Region "timezone"
#End Region

#Region "Wireless Room Sensor"
    ''' <summary>
    ''' PropertiesAttributes for wireless room sensor properties
    '''   temperature-source
    '''   humidity-source
    ''' </summary>
    ''' <param name="propertyAttributes"></param>
    Private Sub GetWirelessRoomSensorPropertiesAttributes(resource As SmartSenseConfigurationResource, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' Each sensor flag gets both a path attribute and a name attribute. As a result,
        ' ShowTemperatureInternalSensorOnRemoteControl is written under wireless-room-sensor as
        ' temperature-source, where the configuration writer emits "Internal" or "External".
        propertyAttributes.AddAttribute(resource.ShowTemperatureInternalSensorOnRemoteControl, New JsonPropertyPathAttribute(WirelessRoomSensorPath))
        propertyAttributes.AddAttribute(resource.ShowHumidityInternalSensorOnRemoteControl, New JsonPropertyPathAttribute(WirelessRoomSensorPath))

        '' Attribute value will provide custom name
        '' Write proper value in proper json to force proper path & name
        propertyAttributes.AddAttribute(resource.ShowTemperatureInternalSensorOnRemoteControl, New JsonPropertyNameAttribute("temperature-source"))
        propertyAttributes.AddAttribute(resource.ShowHumidityInternalSensorOnRemoteControl, New JsonPropertyNameAttribute("humidity-source"))
    End Sub
#End Region

End Class
End Namespace
