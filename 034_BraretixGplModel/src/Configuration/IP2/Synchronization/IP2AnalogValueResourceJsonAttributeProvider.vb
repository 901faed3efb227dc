Imports System.ComponentModel
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Json
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
''' <summary>
''' Json attributes for <see cref="IP2BacnetAnalogValueResource" />.
''' </summary>
Public Class IP2AnalogValueResourceJsonAttributeProvider
    Inherits IP2ObjectValueResourceJsonAttributeProvider

    ''' <summary>
    ''' Applies to IP2BacnetAnalogValueResource and any type derived from it.
    ''' </summary>
    Public Overrides Function CanProvide(objectType As Type) As Boolean
        Return (GetType(IP2BacnetAnalogValueResource).IsAssignableFrom(objectType))
    End Function

    ''' <summary>
    ''' Provides a list of <see cref="ObjectPropertyAttributes" /> for the specified properties
    ''' </summary>
    ''' <param name="container">The <see cref="IObjectPropertyContainer" /> to inspect.</param>
    ''' <param name="propertyAttributes">The <see cref="DynamicAttributesDictionary"/> to fill with attributes.</param>
    Public Overrides Sub GetPropertiesAttributes(container As IObjectPropertyContainer, propertyAttributes As DynamicAttributesDictionary(Of ObjectProperty))
        MyBase.GetPropertiesAttributes(container, propertyAttributes)
        Dim analogValueResource As IP2BacnetAnalogValueResource = TryCast(container, IP2BacnetAnalogValueResource)
        If (analogValueResource IsNot Nothing) Then
            ' ObjectUnit gets two attributes on the same property: the "units" name here and an
            ' enum representation map below.
            propertyAttributes.AddAttribute(analogValueResource.ObjectUnit, New JsonPropertyNameAttribute("units"))
            propertyAttributes.AddAttribute(analogValueResource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
            propertyAttributes.AddAttribute(analogValueResource.DefaultValue, New JsonPropertyNameAttribute("default-value"))
            'Set the property attribute to quantity unit map
            Dim enumMapper As [Shared].Tools.EnumMemberRepresentationMapper = analogValueResource.DevicePlatform.DefaultEnumMemberRepresentationMapper
            propertyAttributes.AddAttribute(analogValueResource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(enumMapper.GetMap(analogValueResource.ObjectUnit.ValueType)))
        End If
    End Sub

End Class
End Namespace
