' Adds the JSON mapping for IP2BacnetPidAnalogValueResource on top of the value-resource mapping.
' The provider hides ValueType, names units, COV increment and default value, and attaches the
' device platform's enum representation map to ObjectUnit so the unit is written and read as that
' platform's text. The reader and writer only narrow the handled type and bind this provider.
Imports Braretix.Shared
Imports Braretix.Shared.Properties

Namespace Configuration.IP2.Synchronization
    Public Class IP2PidAnalogValueResourceJsonAttributeProvider
        Inherits IP2ObjectValueResourceJsonAttributeProvider

        Public Overrides Function CanProvide(objectType As System.Type) As Boolean
            ' Claims only PID analog value resources and their subclasses.
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function

        Public Overrides Sub GetPropertiesAttributes(container As Properties.IObjectPropertyContainer, propertyAttributes As Properties.DynamicAttributesDictionary(Of Properties.ObjectProperty))
            MyBase.GetPropertiesAttributes(container, propertyAttributes)

            Dim avPidResource = TryCast(container, IP2BacnetPidAnalogValueResource)
            If avPidResource IsNot Nothing Then
                propertyAttributes.AddAttribute(avPidResource.ValueType, New JsonVisibleAttribute(False))
                ' ObjectUnit gets two attributes: this JSON name and, further down, a
                ' representation map.
                propertyAttributes.AddAttribute(avPidResource.ObjectUnit, New JsonPropertyNameAttribute("units"))
                propertyAttributes.AddAttribute(avPidResource.CovIncrement, New JsonPropertyNameAttribute("cov-increment"))
                propertyAttributes.AddAttribute(avPidResource.DefaultValue, New JsonPropertyNameAttribute("default-value"))

                ' The mapper comes from the resource's own DevicePlatform, so the unit text can
                ' differ between platforms.
                Dim mapper = avPidResource.DevicePlatform.DefaultEnumMemberRepresentationMapper

                ' GetMap is keyed by the unit property's value type, so the map covers that enum's
                ' members.
                propertyAttributes.AddAttribute(avPidResource.ObjectUnit, New JsonEnumMemberRepresentationMapAttribute(mapper.GetMap(avPidResource.ObjectUnit.ValueType)))
            End If
        End Sub
    End Class

    <ObjectAttributeProvider(GetType(IP2PidAnalogValueResourceJsonAttributeProvider))>
    Public Class IP2PidAnalogValueResourceBacnetJsonReader
        Inherits IP2ObjectValueResourceBacnetJsonReader

        Public Overloads Property ObjectToRead() As IP2BacnetPidAnalogValueResource
            Set(value As IP2BacnetPidAnalogValueResource)
                MyBase.ObjectToRead = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToRead, IP2BacnetPidAnalogValueResource)
            End Get
        End Property

        ''' <summary>
        ''' Narrows the reader to PID analog value resources; the read steps are all inherited.
        ''' </summary>
        Public Overrides Function CanRead(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function

    End Class

    <ObjectAttributeProvider(GetType(IP2PidAnalogValueResourceJsonAttributeProvider))>
    Public Class IP2PidAnalogValueResourceBacnetJsonWriter
        Inherits IP2ObjectValueResourceBacnetJsonWriter

        Public Overloads Property ObjectToWrite() As IP2BacnetPidAnalogValueResource
            Set(value As IP2BacnetPidAnalogValueResource)
                MyBase.ObjectToWrite = value
            End Set
            Get
                Return DirectCast(MyBase.ObjectToWrite, IP2BacnetPidAnalogValueResource)
            End Get
        End Property

        ''' <summary>
        ''' Narrows the writer the same way; all write steps are inherited.
        ''' </summary>
        Public Overrides Function CanWrite(objectType As System.Type) As Boolean
            Return GetType(IP2BacnetPidAnalogValueResource).IsAssignableFrom(objectType)
        End Function

    End Class
End Namespace
