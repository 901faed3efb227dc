' Writes an EnOceanDeviceResource to XML through the IP resource writer, overriding only how
' single properties are written. Properties marked non-operational are skipped, DeviceType is
' written as its equipment profile instead of its raw value, and every other property goes to the
' base writer.
Imports System.Reflection
Imports System.Xml
Imports Braretix.Shared.Properties
Imports Braretix.Gpl.Model.Configuration.IP
Imports Braretix.Shared.Xml

Namespace Model.Configuration.IP.EnOcean

    ''' <summary>
    ''' Class serializing an instance of <see cref="EnOceanDeviceResource"/> to an XML node.
    ''' </summary>
    Public Class EnOceanDeviceResourceXmlWriter
        Inherits IPResourceXmlWriter


        ''' <summary>
        ''' Gets or sets the <see cref="EnOceanDeviceResource"/> to write.
        ''' </summary>
        Public Overloads Property ObjectToWrite As EnOceanDeviceResource
            Get
                Return DirectCast(MyBase.ObjectToWrite, EnOceanDeviceResource)
            End Get
            Set(value As EnOceanDeviceResource)
                MyBase.ObjectToWrite = value
            End Set
        End Property

        ''' <see cref="[Shared].Properties.ObjectXmlWriter.DefaultXmlTypeNameResolver"/>
        Protected Overrides ReadOnly Property DefaultXmlTypeNameResolver As [Shared].Properties.XmlTypeNameResolver
            Get
                Return New [Shared].Properties.XmlTypeNameResolver(Assembly.GetExecutingAssembly())
            End Get
        End Property

        ''' <see cref="[Shared].Properties.ObjectXmlWriter.CanWrite(Type)" />
        Public Overrides Function CanWrite(objectType As Type) As Boolean
            Return GetType(EnOceanDeviceResource).IsAssignableFrom(objectType)
        End Function

        ''' <see cref="[Shared].Properties.ObjectXmlWriter.WritePropertyToXmlNode(ObjectProperty, XmlNode)" />
        Protected Overrides Sub WritePropertyToXmlNode(prop As ObjectProperty, node As XmlNode)

            ' filter non-operational properties
            Dim operationalAttribute As OperationalAttribute = prop.GetAttribute(Of OperationalAttribute)()
            ' Only properties that carry the attribute with Operational set to false are dropped;
            ' properties without the attribute are written.
            If operationalAttribute IsNot Nothing AndAlso Not operationalAttribute.Operational Then
                ' don't write the property
                Return
            End If

            If prop Is ObjectToWrite.DeviceType Then
                ' The next line reads EquipmentProfile from this result, so this path needs a
                ' device type that the profile manager knows.
                Dim deviceInfo As Common.EnOceanDeviceInfo = Common.EnOceanDeviceProfileManager.GetDeviceInfo(ObjectToWrite.DeviceType.Value)
                ' The value goes into a Configuration child element named after the property's XML
                ' name, with dashes stripped from the profile, e.g. "A5-02-05" is written as
                ' "A50205".
                XmlTools.WriteElementValueFromPath(node, "Configuration\" & XmlAttributeResolver.GetXmlPropertyName(prop), deviceInfo.EquipmentProfile.Replace("-", ""))
            Else
                ' Every property other than DeviceType keeps the inherited IP resource output.
                MyBase.WritePropertyToXmlNode(prop, node)
            End If
        End Sub
    End Class
End Namespace
