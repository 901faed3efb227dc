' Supplies the JSON attributes for a trend log resource: which properties are hidden and which
' JSON names the others use. The trend log BACnet reader names this class as its provider and
' finds properties such as LogInterval by the names set here. Renaming an entry therefore changes
' what that reader looks for.
Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
''' <summary>
''' Json attributes for <see cref="IP2BacnetTrendLogResource" />.
''' </summary>
Public Class IP2TrendLogResourceJsonAttributeProvider
    Inherits IP2ObjectResourceJsonAttributeProvider

    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return (GetType(IP2BacnetTrendLogResource).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Provides a list of <see cref="ObjectPropertyAttributes" /> for the specified properties
    ''' </summary>
    ''' <param name="container">The <see cref="IObjectPropertyContainer" /> to inspect.</param>
    ''' <param name="propertyAttributes">The <see cref="DynamicAttributesDictionary"/> to fill with attributes.</param>
    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        ' Base attributes are added first. The entries below are added only when the container is
        ' a trend log resource; otherwise it gets just the base attributes.
        MyBase.GetPropertiesAttributes(container, propertyAttributes)
        Dim trendLogResource As IP2BacnetTrendLogResource = TryCast(container, IP2BacnetTrendLogResource)
        If (trendLogResource IsNot Nothing) Then
            ' These five properties get a JsonVisibleAttribute of False and no JSON name.
            propertyAttributes.AddAttribute(trendLogResource.ReportableDeviceInstance, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(trendLogResource.ReportableObjectInstance, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(trendLogResource.ReportableProperty, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(trendLogResource.ReportableNotificationsEnabled, New JsonVisibleAttribute(False))
            propertyAttributes.AddAttribute(trendLogResource.DescriptionSynchronizeWithOwner, New JsonVisibleAttribute(False))

            ' Eleven properties get explicit JSON names. The BACnet reader uses "logging-interval"
            ' and "interval-offset" to find the two values it divides by 100.
            propertyAttributes.AddAttribute(trendLogResource.Source, New JsonPropertyNameAttribute("source-reference"))
            propertyAttributes.AddAttribute(trendLogResource.LoggingEnabled, New JsonPropertyNameAttribute("enable"))
            propertyAttributes.AddAttribute(trendLogResource.LoggingType, New JsonPropertyNameAttribute("logging-type"))
            propertyAttributes.AddAttribute(trendLogResource.BufferSize, New JsonPropertyNameAttribute("buffer-size"))
            propertyAttributes.AddAttribute(trendLogResource.StopWhenFull, New JsonPropertyNameAttribute("stop-when-full"))
            propertyAttributes.AddAttribute(trendLogResource.CovResubscriptionInterval, New JsonPropertyNameAttribute("cov-subscription-time"))
            propertyAttributes.AddAttribute(trendLogResource.CovIncrement, New JsonPropertyNameAttribute("client-cov-increment"))
            propertyAttributes.AddAttribute(trendLogResource.LogInterval, New JsonPropertyNameAttribute("logging-interval"))
            propertyAttributes.AddAttribute(trendLogResource.FallbackPollInterval, New JsonPropertyNameAttribute("fallback-polling-interval"))
            propertyAttributes.AddAttribute(trendLogResource.AlignIntervals, New JsonPropertyNameAttribute("align-intervals"))
            propertyAttributes.AddAttribute(trendLogResource.IntervalOffset, New JsonPropertyNameAttribute("interval-offset"))
            ' AlarmProperty may be Nothing, and in that case no "alarm" name is added.
            If (trendLogResource.AlarmProperty IsNot Nothing) Then
                propertyAttributes.AddAttribute(trendLogResource.AlarmProperty, New JsonPropertyNameAttribute("alarm"))
            End If
        End If
    End Sub
End Class
End Namespace
